''' <summary>
''' The fiscalisation service's VAT identification of each tax rate (FiscalisationVatId table:
''' Rate, VatId), kept for when the service can't be asked.
''' </summary>
Public Class cFiscalisationVatId
    Inherits cRecordset

    Public Class cFiscalisationVatIdRec

        Public m_bError As Boolean
        Public m_dRate As Double
        Public m_lId As Long
        Public m_szError As String = String.Empty

        ''' <summary>
        ''' Takes the service's answer: the identification as a bare number, or an object with a
        ''' field whose name holds "VatIdentification" (else "Id"). Sets m_bError when it has none.
        ''' </summary>
        Public Sub Decode(ByVal szData As String)
            Try
                Dim objToken As Newtonsoft.Json.Linq.JToken = Newtonsoft.Json.Linq.JToken.Parse(If(szData, String.Empty).Trim)
                If TypeOf objToken Is Newtonsoft.Json.Linq.JObject Then
                    Dim arrProps = CType(objToken, Newtonsoft.Json.Linq.JObject).Properties
                    Dim objProp = If(arrProps.FirstOrDefault(Function(p) p.Name.IndexOf("VatIdentification", StringComparison.OrdinalIgnoreCase) >= 0),
                                     arrProps.FirstOrDefault(Function(p) String.Equals(p.Name, "Id", StringComparison.OrdinalIgnoreCase)))
                    objToken = If(objProp Is Nothing, Nothing, objProp.Value)
                End If
                If objToken Is Nothing OrElse objToken.Type = Newtonsoft.Json.Linq.JTokenType.Null Then Throw New FormatException("No VAT Identification")
                m_lId = objToken.ToObject(Of Long)()
            Catch ex As Exception
                m_bError = True
                m_szError = ex.Message
            End Try
        End Sub

    End Class

    Public Sub New()
        MyBase.New("FiscalisationVatId")
    End Sub

    Private Function FindRate(ByVal dRate As Double) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE Rate=@p0", False, dRate) AndAlso Not EOF
    End Function

    ''' <summary>The stored identification of a rate; m_bError set when none is stored.</summary>
    Public Function GetVatId(ByVal dRate As Double) As cFiscalisationVatIdRec
        Dim objRec As New cFiscalisationVatIdRec With {.m_dRate = dRate}
        If FindRate(dRate) Then
            objRec.m_lId = LongValue("VatId")
        Else
            objRec.m_bError = True
            objRec.m_szError = "No VAT Id For Rate " & dRate
        End If
        Close()
        Return objRec
    End Function

    Public Function UpdateVatId(ByVal dRate As Double, ByVal lVatId As Long) As Boolean
        If Not FindRate(dRate) Then
            AddNew()
            SetFields("Rate", dRate)
        End If
        SetFields("VatId", lVatId)
        Dim bOK As Boolean = Update()
        Close()
        Return bOK
    End Function

End Class
