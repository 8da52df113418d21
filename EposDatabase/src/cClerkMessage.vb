''' <summary>The clerks' messages: one row a message (its text is a file named by FileName), received from head office or sent.</summary>
Public Class cClerkMessage
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ClerkMessages")
    End Sub

    ''' <summary>
    ''' Stores a message of clerk lClerkNo, received (bFromStockNet) or sent; a message whose file is already
    ''' stored is written over. True when the row is written.
    ''' </summary>
    Public Function AddClerkMsg(ByVal lClerkNo As Long, ByVal objMsg As cClerkMsgRec, ByVal bFromStockNet As Boolean) As Boolean
        If MoveToRow(Me, "FileName", objMsg.m_szFileName) Then
            Edit()
        Else
            AddNew()
        End If
        SetFields("ClerkNo", lClerkNo)
        SetFields("FileName", objMsg.m_szFileName)
        SetFields("FromStockNet", bFromStockNet)
        SetFields("FromUser", objMsg.m_szFrom)
        SetFields("Subject", objMsg.m_szSubject)
        SetFields("Received", objMsg.m_dtDateTime)
        SetFields("HasRead", objMsg.m_bHasRead)
        Dim bOK As Boolean = Update()
        If bOK Then objMsg.m_lID = LongValue("ID")
        Close()
        Return bOK
    End Function

    ''' <summary>How many received messages of the clerk are unread; bPrompt is set when there are any.</summary>
    Public Shared Function CheckForPrompt(ByVal lClerkID As Long, ByRef bPrompt As Boolean) As Long
        Dim lCount As Long = 0
        Dim objRs As New cClerkMessage
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                If objRs.LongValue("ClerkNo") = lClerkID AndAlso objRs.BoolValue("FromStockNet") AndAlso Not objRs.BoolValue("HasRead") Then lCount += 1
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        bPrompt = lCount > 0
        Return lCount
    End Function

End Class
