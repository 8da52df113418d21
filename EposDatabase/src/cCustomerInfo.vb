''' <summary>
''' A customer (account, ledger or delivery customer) as the till shows and prints it. A sale's
''' customer-details line carries one as JSON, read back by DecodeString.
''' </summary>
Public Class cCustomerInfo

    Public m_dBalance As Double
    Public m_dtBookingDate As Date
    Public m_dtDOB As Date
    Public m_lBillRef As Long
    Public m_lCustomerNo As Long
    Public m_szAddress1 As String
    Public m_szAddress2 As String
    Public m_szAddress3 As String
    Public m_szAddress4 As String
    Public m_szCompanyName As String
    Public m_szContactName As String
    Public m_szEmail As String
    Public m_szFax As String
    Public m_szFirstName As String
    Public m_szLastName As String
    Public m_szLocation As String
    Public m_szMobile As String
    Public m_szPhone As String
    Public m_szPostCode As String
    Public m_szTitle As String
    Public m_arrDietReq() As cDietRequirementsRec

    Public Class cDietRequirementsRec
        ''' <summary>The allergen or dietary requirement.</summary>
        Public m_lOffset As Long
        ''' <summary>How the customer's scheme holds the requirement.</summary>
        Public m_eRule As Integer
    End Class

    Public Property CardNo As String = String.Empty
    Public Property BuildingName As String = String.Empty

    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property Address1 As String
        Get
            Return If(m_szAddress1, String.Empty)
        End Get
    End Property

    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property Address2 As String
        Get
            Return If(m_szAddress2, String.Empty)
        End Get
    End Property

    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property Address3 As String
        Get
            Return If(m_szAddress3, String.Empty)
        End Get
    End Property

    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property Address4 As String
        Get
            Return If(m_szAddress4, String.Empty)
        End Get
    End Property

    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property PostCode As String
        Get
            Return If(m_szPostCode, String.Empty)
        End Get
    End Property

    ''' <summary>The phone number, else the mobile.</summary>
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property PhoneNo As String
        Get
            Return If(String.IsNullOrEmpty(m_szPhone), If(m_szMobile, String.Empty), m_szPhone)
        End Get
    End Property

    ''' <summary>Title, first and last name; else the contact name, else the company.</summary>
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property FormattedName As String
        Get
            Dim szName As String = String.Join(" ", {m_szTitle, m_szFirstName, m_szLastName}.Where(Function(sz) Not String.IsNullOrEmpty(sz)).Select(Function(sz) sz.Trim))
            If szName.Length > 0 Then Return szName
            If Not String.IsNullOrEmpty(m_szContactName) Then Return m_szContactName
            Return If(m_szCompanyName, String.Empty)
        End Get
    End Property

    ''' <summary>The offsets of the customer's dietary requirements, separated by commas.</summary>
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property DietReqData As String
        Get
            If m_arrDietReq Is Nothing Then Return String.Empty
            Return String.Join(",", m_arrDietReq.Where(Function(o) o IsNot Nothing).Select(Function(o) o.m_lOffset))
        End Get
    End Property

    ''' <summary>Takes the customer a details line's JSON holds; other text leaves it as it is.</summary>
    Public Sub DecodeString(ByVal szEncoded As String)
        cUtilities.PopulateFromJSON(szEncoded, Me)
    End Sub

End Class
