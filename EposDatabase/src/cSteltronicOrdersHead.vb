''' <summary>The orders a Steltronic system has posted to this till (SteltronicOrdersHead table: a row an order, kept until the end of day).</summary>
Public Class cSteltronicOrdersHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("SteltronicOrdersHead")
    End Sub

    ''' <summary>Whether an order was taken, and why not.</summary>
    Public Class cAddOrderResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty

    End Class

    ''' <summary>An order as posted: its sender's reference and the JSON it came in.</summary>
    Public Class cSteltronicOrdersHeadRec

        Public m_szJson As String = String.Empty
        Public m_eStatusCode As eStatusCode
        Public Property OrderRef As String = String.Empty

        ' 003 names no member of this enum: it holds only the zero value.
        Public Enum eStatusCode
            None
        End Enum

        ''' <summary>Reads a posted order; its reference is its "senderRef".</summary>
        Public Sub DecodeJson(ByVal szJson As String)
            m_szJson = If(szJson, String.Empty)
            OrderRef = String.Empty
            Try
                Dim objOrder As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(m_szJson)
                Dim objRef As Newtonsoft.Json.Linq.JToken = objOrder("senderRef")
                If objRef IsNot Nothing Then OrderRef = objRef.ToString()
            Catch ex As Newtonsoft.Json.JsonException
                OrderRef = String.Empty
            End Try
        End Sub

    End Class

    ''' <summary>Stores a posted order; an order without a reference, or one already held, is refused.</summary>
    Public Function AddOrder(ByVal szAppPath As String, ByVal objOrder As cSteltronicOrdersHeadRec) As cAddOrderResult
        Dim objResult As New cAddOrderResult
        If objOrder.OrderRef.Length = 0 Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("No Order Reference")
        ElseIf Query("SELECT * FROM " & TableName & " WHERE OrderRef=@p0", False, objOrder.OrderRef) AndAlso Not EOF Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("Order Already Received")
        Else
            AddNew()
            SetFields("OrderRef", objOrder.OrderRef)
            SetFields("OrderJson", objOrder.m_szJson)
            SetFields("StatusCode", CInt(objOrder.m_eStatusCode))
            SetFields("DateReceived", Date.Now)
            If Not Update() Then
                objResult.m_bError = True
                objResult.m_szError = GetLastError().Description
                cLog.Log(szAppPath, cLog.eLogType.GlobalError, "Steltronic order " & objOrder.OrderRef & " not stored: " & objResult.m_szError)
            End If
        End If
        Close()
        Return objResult
    End Function

    ''' <summary>Takes an order off once it is on a sale (its row, by the JSON it came in); False, logged, when it fails.</summary>
    Public Function DeleteOrder(ByVal szAppPath As String, ByVal szJson As String) As Boolean
        Dim bOK As Boolean = Query("DELETE FROM " & TableName & " WHERE OrderJson=@p0", False, szJson)
        If Not bOK Then cLog.Log(szAppPath, cLog.eLogType.GlobalError, "Steltronic order not taken off: " & GetLastError().Description)
        Close()
        Return bOK
    End Function

End Class
