Imports EposDatabase
Imports SoapApis.GiftCardReference

''' <summary>
''' The gift-card calls made through GiftCardProc: the request's fields are joined by Chr(3) and
''' encrypted with the token, as the service test's are, and the answer's fields come back the
''' same way. A token the service refuses is dropped and one more try made with a new one.
''' </summary>
Partial Public Class cGiftCardRequests

    Private Class cProcResult
        Public m_eErrorCode As eGiftCardErrorCodes = eGiftCardErrorCodes.eError
        Public m_szError As String = String.Empty
        Public m_arrFields As String() = New String() {}

        Public Function Field(ByVal iIndex As Integer) As String
            If iIndex < m_arrFields.Length Then Return m_arrFields(iIndex)
            Return String.Empty
        End Function

        Public Function DateField(ByVal iIndex As Integer) As Date
            Dim dtValue As Date
            If Date.TryParseExact(Field(iIndex), "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtValue) Then Return dtValue
            Return Date.MinValue
        End Function
    End Class

    Private Function GiftCardProc(ByVal eProcType As GiftCardWebService.eNumGiftCardProcType, ByVal ParamArray arrFields() As Object) As cProcResult
        Dim objResult As New cProcResult
        objResult.m_szError = cUsrTxt.Txt("Web Service Error")
        If Not CheckVars(CompanyCode, LocationCode) OrElse Not SetupService().m_bResult Then
            objResult.m_szError = LastException
            Return objResult
        End If
        Dim szData As String = String.Join(Chr(3), New String() {LocationCode, CStr(TerminalNo)}.Concat(arrFields.Select(Function(o) Convert.ToString(o, Globalization.CultureInfo.InvariantCulture))))
        For iTries As Integer = 1 To 2
            Dim objToken As cRequestTokenResult = GetTokenProc()
            If objToken.m_szToken.Length = 0 Then
                objResult.m_szError = If(objToken.m_szError.Length > 0, objToken.m_szError, LastException)
                Exit For
            End If
            Dim objReply As GiftCardWebService.cWebServiceResult = Nothing
            Try
                objReply = m_objService.GiftCardProc(eProcType, objToken.m_szToken, DesEncryption.Encrypt(szData, objToken.m_szToken), cSoapApisGlobals.eLRTransactionFormat.eLRTransactionWinPosV5)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 8200)
            End Try
            If objReply Is Nothing Then
                objResult.m_szError = LastException
                Exit For
            End If
            If objReply.m_iErrorCode = eGiftCardErrorCodes.eInvalidKeyDetails AndAlso iTries = 1 Then
                objToken.m_szToken = String.Empty
                Continue For
            End If
            objResult.m_eErrorCode = CType(objReply.m_iErrorCode, eGiftCardErrorCodes)
            objResult.m_szError = If(objReply.m_szError, String.Empty)
            If Not String.IsNullOrEmpty(objReply.m_szData) Then objResult.m_arrFields = DesEncryption.Decrypt(objReply.m_szData, objToken.m_szToken).Split(Chr(3))
            Exit For
        Next
        Return objResult
    End Function

    ''' <summary>
    ''' A card's details. The answer's fields: balance, expiry, issued, last credited, last used,
    ''' last credit and last use values, credit and debit counts, total credits and debits, clerk,
    ''' issue reason, PLU, location and last-used location.
    ''' </summary>
    Public Function GetGiftCardDetails(ByVal szCardNo As String) As cGetGiftCardDetailsResult
        Dim objProc As cProcResult = GiftCardProc(GiftCardWebService.eNumGiftCardProcType.eGetGiftCardDetails, szCardNo)
        Dim objResult As New cGetGiftCardDetailsResult
        objResult.m_eErrorCode = objProc.m_eErrorCode
        objResult.m_szError = objProc.m_szError
        If objProc.m_eErrorCode = eGiftCardErrorCodes.eNOError Then
            objResult.m_dBalance = cUtilities.StringToDouble(objProc.Field(0))
            objResult.m_dtExpireDate = objProc.DateField(1)
            objResult.m_dtDateIssued = objProc.DateField(2)
            objResult.m_dtDateLastCredited = objProc.DateField(3)
            objResult.m_dtDateLastUsed = objProc.DateField(4)
            objResult.m_dLastCreditValue = cUtilities.StringToDouble(objProc.Field(5))
            objResult.m_dLastUsedValue = cUtilities.StringToDouble(objProc.Field(6))
            objResult.m_iCreditCount = cUtilities.StringToInt(objProc.Field(7))
            objResult.m_iDebitCount = cUtilities.StringToInt(objProc.Field(8))
            objResult.m_dTotalCreditValue = cUtilities.StringToDouble(objProc.Field(9))
            objResult.m_dTotalDebitValue = cUtilities.StringToDouble(objProc.Field(10))
            objResult.m_lClerkID = cUtilities.StringToLong(objProc.Field(11))
            objResult.m_lIssueReasonCode = cUtilities.StringToLong(objProc.Field(12))
            objResult.m_lPluNo = cUtilities.StringToLong(objProc.Field(13))
            objResult.m_szLocation = objProc.Field(14)
            objResult.m_szLastUsedLocation = objProc.Field(15)
        End If
        Return objResult
    End Function

    Private Shared Function CreditDebitResult(ByVal objProc As cProcResult) As cGiftCardCreditDebitResult
        ' The answer's fields: the new balance and the card's expiry; both come with a refusal
        ' (insufficient funds gives the balance left).
        Return New cGiftCardCreditDebitResult With {.m_eErrorCode = objProc.m_eErrorCode, .m_szError = objProc.m_szError, .m_dNewBalance = cUtilities.StringToDouble(objProc.Field(0)), .m_dtExpireDate = objProc.DateField(1)}
    End Function

    ''' <summary>Puts dValue on the card (issue or top-up; a refund takes it back off a sale).</summary>
    Public Function CreditGiftCard(ByVal szCardNo As String, ByVal dValue As Double, ByVal lIssueReasonCode As Long, ByVal lPluNo As Long, ByVal lClerkID As Long, ByVal bIsRefund As Boolean) As cGiftCardCreditDebitResult
        Return CreditDebitResult(GiftCardProc(GiftCardWebService.eNumGiftCardProcType.eCreditGiftCard, szCardNo, dValue, lIssueReasonCode, lPluNo, lClerkID, If(bIsRefund, "1", "0")))
    End Function

    ''' <summary>Takes dValue off the card (a refund puts it back).</summary>
    Public Function DebitGiftCard(ByVal szCardNo As String, ByVal dValue As Double, ByVal lClerkID As Long, ByVal bIsRefund As Boolean) As cGiftCardCreditDebitResult
        Return CreditDebitResult(GiftCardProc(GiftCardWebService.eNumGiftCardProcType.eDebitGiftCard, szCardNo, dValue, lClerkID, If(bIsRefund, "1", "0")))
    End Function

End Class
