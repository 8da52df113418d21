Imports System.Reflection
Imports EposDatabase

''' <summary>
''' A card terminal's receipt as its XML gives it: the card and transaction details, the texts to
''' keep, the header and footer lines and whether the customer signs. CreateVerifoneReceipt lays
''' it out for the receipt printer.
''' </summary>
Public Class cEFTReceipt

    Public Enum eReceiptType
        Unknown
        MerchantReceipt
        CustomerReceipt
    End Enum

    Public Enum eTransactionType
        Unknown
        EMV
    End Enum

    Public Property ReceiptType As eReceiptType
    Public Property TransactionType As eTransactionType
    Public Property SignatureRequired As Boolean
    ''' <summary>Set when the receipt is printed again.</summary>
    Public m_bDuplicate As Boolean
    Public m_dAmount As Double
    Public m_dTotal As Double
    Public Property HeaderLines As New List(Of String)
    Public Property FooterLines As New List(Of String)

    Public Property CopyText As String = String.Empty
    Public Property CurrencyAbbreviation As String = String.Empty
    Public Property CardScheme As String = String.Empty
    Public Property PAN As String = String.Empty
    Public Property ExpiryDate As String = String.Empty
    Public Property TxnType As String = String.Empty
    Public Property CaptureMethod As String = String.Empty
    Public Property CreditDebitMessage As String = String.Empty
    Public Property CVM As String = String.Empty
    Public Property KeepText1 As String = String.Empty
    Public Property KeepText2 As String = String.Empty
    Public Property PTID As String = String.Empty
    Public Property MID As String = String.Empty
    Public Property TID As String = String.Empty
    Public Property TransactionDate As String = String.Empty
    Public Property TransactionTime As String = String.Empty
    Public Property EFTSN As String = String.Empty
    Public Property TokenID As String = String.Empty
    Public Property TokenRegistrationResult As String = String.Empty
    Public Property AuthCode As String = String.Empty
    Public Property Reference As String = String.Empty
    Public Property AID As String = String.Empty
    Public Property AppEff As String = String.Empty
    Public Property AppSeq As String = String.Empty

    ''' <summary>
    ''' Reads the receipt XML: each element named as a text property (CardScheme, PAN, AuthCode
    ''' ...) fills it, HeaderLine and FooterLine elements add lines, and ReceiptType,
    ''' TransactionType, Amount, Total and SignatureRequired are read as their kinds. XML that does
    ''' not load is logged and leaves the receipt Unknown, so nothing prints.
    ''' </summary>
    Public Sub DecodeXML(ByVal szXML As String, ByVal eLogID As cLog.eLogType, ByVal szAppPath As String)
        Dim objDoc As New Xml.XmlDocument
        Try
            objDoc.LoadXml(szXML)
        Catch ex As Exception
            cLog.Log(szAppPath, eLogID, "cEFTReceipt.DecodeXML: " & ex.Message)
            Exit Sub
        End Try

        For Each objNode As Xml.XmlNode In objDoc.SelectNodes("//*")
            If objNode.ChildNodes.Count > 1 OrElse (objNode.FirstChild IsNot Nothing AndAlso objNode.FirstChild.NodeType = Xml.XmlNodeType.Element) Then Continue For
            Dim szValue As String = objNode.InnerText.Trim
            Select Case objNode.LocalName.ToUpperInvariant
                Case "RECEIPTTYPE"
                    If szValue.ToUpperInvariant.StartsWith("MERCHANT") Then
                        ReceiptType = eReceiptType.MerchantReceipt
                    ElseIf szValue.ToUpperInvariant.StartsWith("CUSTOMER") Then
                        ReceiptType = eReceiptType.CustomerReceipt
                    End If
                Case "TRANSACTIONTYPE"
                    TransactionType = If(szValue.ToUpperInvariant = "EMV", eTransactionType.EMV, eTransactionType.Unknown)
                Case "AMOUNT"
                    m_dAmount = cUtilities.StringToDouble(szValue)
                Case "TOTAL"
                    m_dTotal = cUtilities.StringToDouble(szValue)
                Case "SIGNATUREREQUIRED"
                    SignatureRequired = cUtilities.StringToBool(szValue)
                Case "HEADERLINE"
                    HeaderLines.Add(szValue)
                Case "FOOTERLINE"
                    FooterLines.Add(szValue)
                Case Else
                    Dim objProperty As PropertyInfo = GetType(cEFTReceipt).GetProperty(objNode.LocalName, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                    If objProperty IsNot Nothing AndAlso objProperty.PropertyType Is GetType(String) Then objProperty.SetValue(Me, szValue, Nothing)
            End Select
        Next
    End Sub

End Class
