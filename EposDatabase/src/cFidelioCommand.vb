''' <summary>
''' One exchange with a Fidelio hotel system. Link start and stop go as FIAS records (STX, the
''' record type, "|" then each field as its two-letter id and value, "|", ETX); room enquiries and
''' postings go as XML (a root element with the fields as attributes, framed by STX and ETX).
''' Replies of either kind are decoded into their fields, read by name.
''' </summary>
Public Class cFidelioCommand

    Private Const STX As Char = ChrW(2)
    Private Const ETX As Char = ChrW(3)

    Private m_szRecord As String = String.Empty
    Private ReadOnly m_arrSend As New List(Of KeyValuePair(Of String, String))
    Private ReadOnly m_colFields As New Dictionary(Of String, ArrayList)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The charge posted under one of the hotel's six sales subtotals.</summary>
    Public Class cRoomChargeItem
        Public m_iChargeCode As Integer
        Public m_dValue As Decimal

        Public Sub New(ByVal iChargeCode As Integer, ByVal dValue As Decimal)
            m_iChargeCode = iChargeCode
            m_dValue = dValue
        End Sub

        Public Sub AddValue(ByVal dValue As Decimal)
            m_dValue += dValue
        End Sub
    End Class

    Private Shared Function Stamp() As String
        Return "|DA" & Date.Now.ToString("yyMMdd") & "|TI" & Date.Now.ToString("HHmmss") & "|"
    End Function

    Public Sub InitLinkStartCommand()
        m_szRecord = STX & "LS" & Stamp() & ETX
    End Sub

    Public Sub InitLinkStopCommand()
        m_szRecord = STX & "LE" & Stamp() & ETX
    End Sub

    ''' <summary>The FIAS record to send.</summary>
    Public ReadOnly Property SendString As String
        Get
            Return m_szRecord
        End Get
    End Property

    Private Sub AddSend(ByVal szName As String, ByVal objValue As Object)
        m_arrSend.Add(New KeyValuePair(Of String, String)(szName, cUtilities.ObjectToString(objValue)))
    End Sub

    Private Sub InitXML(ByVal szSiteID As String, ByVal iEcrNo As Integer, ByVal iPostingNo As Integer, ByVal szRoomNo As String)
        m_arrSend.Clear()
        AddSend("RoomNum", szRoomNo)
        AddSend("PostNum", iPostingNo)
        AddSend("WSNum", iEcrNo)
        AddSend("SalesOutlet", szSiteID)
        AddSend("Date", Date.Now.ToString("yyMMdd"))
        AddSend("Time", Date.Now.ToString("HHmmss"))
    End Sub

    Public Sub InitRoomEnquiry(ByVal szSiteID As String, ByVal iEcrNo As Integer, ByVal iPostingNo As Integer, ByVal szRoomNo As String)
        InitXML(szSiteID, iEcrNo, iPostingNo, szRoomNo)
    End Sub

    ''' <summary>A posting of the charges (cRoomChargeItem by sales subtotal) to the guest's room, amounts in pence.</summary>
    Public Sub InitPostingEnquiry(ByVal szSiteID As String, ByVal iEcrNo As Integer, ByVal iPostingNo As Integer, ByVal iGuestNo As Integer, ByVal szRoomNo As String, ByVal lCheckNo As Long, ByVal arrRoomItems As SortedList)
        InitXML(szSiteID, iEcrNo, iPostingNo, szRoomNo)
        AddSend("GuestNum", iGuestNo)
        AddSend("CheckNum", lCheckNo)
        Dim dTotal As Decimal = 0
        If arrRoomItems IsNot Nothing Then
            For Each objItem As cRoomChargeItem In arrRoomItems.Values
                AddSend("Subtotal" & objItem.m_iChargeCode, Math.Round(objItem.m_dValue * 100))
                dTotal += objItem.m_dValue
            Next
        End If
        AddSend("TotalAmount", Math.Round(dTotal * 100))
    End Sub

    ''' <summary>The XML message: a root element (the tag given, with any namespace) holding the fields as attributes.</summary>
    Public Function XMLSendString(ByVal szRootTag As String) As String
        Dim objXml As New System.Text.StringBuilder("<?xml version=""1.0""?><" & szRootTag)
        For Each objField As KeyValuePair(Of String, String) In m_arrSend
            objXml.Append(" " & objField.Key & "=""" & cUtilities.FormatXML(objField.Value) & """")
        Next
        objXml.Append("/>")
        Return STX & objXml.ToString() & ETX
    End Function

    Private Sub AddField(ByVal szName As String, ByVal szValue As String)
        If Not m_colFields.ContainsKey(szName) Then m_colFields(szName) = New ArrayList
        m_colFields(szName).Add(szValue)
    End Sub

    ''' <summary>Reads a FIAS reply record into its fields (by two-letter id).</summary>
    Public Sub Decode(ByVal szData As String)
        m_colFields.Clear()
        Dim arrParts() As String = cUtilities.StringtoString(szData).Trim(STX, ETX).Split("|"c)
        For i As Integer = 1 To arrParts.Length - 1
            If arrParts(i).Length >= 2 Then AddField(arrParts(i).Substring(0, 2), arrParts(i).Substring(2))
        Next
    End Sub

    ''' <summary>Reads an XML reply into its fields: every attribute and every element's text, by name.</summary>
    Public Sub DecodeXML(ByVal szData As String)
        m_colFields.Clear()
        Dim objDoc As New Xml.XmlDocument
        Try
            objDoc.LoadXml(cUtilities.StringtoString(szData).Trim(STX, ETX, " "c))
        Catch ex As Xml.XmlException
            Return
        End Try
        For Each objNode As Xml.XmlNode In objDoc.SelectNodes("//*")
            For Each objAttribute As Xml.XmlAttribute In objNode.Attributes
                If Not objAttribute.Name.StartsWith("xmlns") Then AddField(objAttribute.LocalName, objAttribute.Value)
            Next
            If objNode.ChildNodes.Count = 1 AndAlso objNode.FirstChild.NodeType = Xml.XmlNodeType.Text Then AddField(objNode.LocalName, objNode.InnerText)
        Next
    End Sub

    Public Function GetString(ByVal szName As String) As String
        Return GetArrayString(szName, 0)
    End Function

    ''' <summary>Every value the reply holds under the name.</summary>
    Public Function GetStringArray(ByVal szName As String) As ArrayList
        If m_colFields.ContainsKey(szName) Then Return m_colFields(szName)
        Return New ArrayList
    End Function

    Public Function GetArrayString(ByVal szName As String, ByVal iIndex As Integer) As String
        Dim arrValues As ArrayList = GetStringArray(szName)
        If iIndex < 0 OrElse iIndex >= arrValues.Count Then Return String.Empty
        Return CStr(arrValues(iIndex))
    End Function

End Class
