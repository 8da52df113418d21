''' <summary>
''' Puts values in place of the {NAME} markers in a printed text: from a list of names and
''' values, or for a footer the sale total, the clerk, the room and the feedback ID.
''' </summary>
Public Class cStringVarReplacer
    Public Enum eStringReplaceType
        eStrReplace_Footer
    End Enum

    Public Class cReplaceItem
        Public Sub New(ByVal szName As String, ByVal szValue As String)
            m_szName = szName
            m_szValue = szValue
        End Sub

        Public m_szName As String
        Public m_szValue As String
    End Class

    ''' <summary>Each {NAME} of the list in szText, in any letter case, becomes its value.</summary>
    Public Shared Function ReplaceString(ByVal szText As String, ByVal arrValues As ArrayList) As String
        If String.IsNullOrEmpty(szText) OrElse arrValues Is Nothing Then Return If(szText, String.Empty)
        For Each objItem As cReplaceItem In arrValues
            szText = Text.RegularExpressions.Regex.Replace(szText, Text.RegularExpressions.Regex.Escape("{" & objItem.m_szName & "}"),
                                                           If(objItem.m_szValue, String.Empty).Replace("$", "$$"),
                                                           Text.RegularExpressions.RegexOptions.IgnoreCase)
        Next
        Return szText
    End Function

    ''' <summary>
    ''' A footer's markers: {TOTAL} (the sale total to two places), {CLERKID}, {CLERKDESC},
    ''' {ROOMNO}, {ROOMNAME} and {FEEDBACKID}.
    ''' </summary>
    Public Shared Function ReplaceString(ByVal eType As eStringReplaceType, ByVal szText As String, ByVal dTotal As Double, ByVal lClerkID As Long,
                                         ByVal szClerk As String, ByVal szRoomNo As String, ByVal szRoomName As String, ByVal szFeedBackID As String) As String
        Dim arrValues As New ArrayList From {
            New cReplaceItem("TOTAL", dTotal.ToString("0.00")),
            New cReplaceItem("CLERKID", CStr(lClerkID)),
            New cReplaceItem("CLERKDESC", szClerk),
            New cReplaceItem("ROOMNO", szRoomNo),
            New cReplaceItem("ROOMNAME", szRoomName),
            New cReplaceItem("FEEDBACKID", szFeedBackID)}
        Return ReplaceString(szText, arrValues)
    End Function
End Class
