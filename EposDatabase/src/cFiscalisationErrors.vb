''' <summary>
''' Fiscal documents the fiscalisation service refused or couldn't be reached for
''' (FiscalisationErrors table): each row names the document's JSON file under Fiscal\Failed and
''' what it needs to be sent again. A document it took is kept under Fiscal\Sent.
''' </summary>
Public Class cFiscalisationErrors
    Inherits cRecordset

    Public Class cFiscalisationErrorsRec

        Public m_lID As Long
        Public Property ClientId As String = String.Empty
        ''' <summary>The fiscal document number; empty until the service gave one.</summary>
        Public Property DocNo As String = String.Empty
        Public Property DocRevision As Long
        Public Property DocStartTime As Long
        ''' <summary>The kind of document to create again (the service's document type).</summary>
        Public Property DocType As Integer
        Public Property ErrorMessage As String = String.Empty
        ''' <summary>The JSON file's name under Fiscal\Failed.</summary>
        Public Property FileName As String = String.Empty

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lID = objRs.LongValue("ID")
            ClientId = objRs.StringValue("ClientId")
            DocNo = objRs.StringValue("DocNo")
            DocRevision = objRs.LongValue("DocRevision")
            DocStartTime = objRs.LongValue("DocStartTime")
            DocType = objRs.IntValue("DocType")
            ErrorMessage = objRs.StringValue("ErrorMessage")
            FileName = objRs.StringValue("FileName")
        End Sub

        ''' <summary>Writes the record to its row (a new row when it has none yet).</summary>
        Public Function Update() As Boolean
            Dim objRs As New cFiscalisationErrors
            If m_lID = 0 OrElse Not objRs.FindID(m_lID) Then objRs.AddNew()
            objRs.SetFields("ClientId", ClientId)
            objRs.SetFields("DocNo", DocNo)
            objRs.SetFields("DocRevision", DocRevision)
            objRs.SetFields("DocStartTime", DocStartTime)
            objRs.SetFields("DocType", DocType)
            objRs.SetFields("ErrorMessage", ErrorMessage)
            objRs.SetFields("FileName", FileName)
            Dim bOK As Boolean = objRs.Update()
            If bOK Then m_lID = objRs.LongValue("ID")
            objRs.Close()
            Return bOK
        End Function

        ''' <summary>Removes the record and its document file (once the document went through).</summary>
        Public Function Delete(ByVal szAppPath As String) As Boolean
            cUtilities.DeleteFile(szAppPath & "Fiscal\Failed\" & FileName)
            Return (New cFiscalisationErrors).DeleteID(m_lID)
        End Function

    End Class

    Public Sub New()
        MyBase.New("FiscalisationErrors")
    End Sub

    Private Function FindID(ByVal lID As Long) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE ID=@p0", False, lID) AndAlso Not EOF
    End Function

    Private Function DeleteID(ByVal lID As Long) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE ID=@p0", False, lID)
    End Function

    ''' <summary>
    ''' Keeps a document the service refused: its JSON under Fiscal\Failed and a row to send it
    ''' again from (a document of eRequestedType is created anew when it got no number).
    ''' </summary>
    Public Function AddError(ByVal szAppPath As String, ByVal szError As String, ByVal szDocumentJson As String, ByVal eDocumentType As Integer,
                             ByVal szClientId As String, ByVal szDocNo As String, ByVal lDocRevision As Long, ByVal lDocStartTime As Long,
                             ByVal eRequestedType As Integer) As Boolean
        Dim objRec As New cFiscalisationErrorsRec With {.ClientId = If(szClientId, String.Empty), .DocNo = If(szDocNo, String.Empty),
            .DocRevision = lDocRevision, .DocStartTime = lDocStartTime, .DocType = eRequestedType, .ErrorMessage = If(szError, String.Empty),
            .FileName = Guid.NewGuid.ToString("N") & ".json"}
        LogDocument(szAppPath, "Failed", szError, eDocumentType, objRec)
        If Not KeepDocument(szAppPath & "Fiscal\Failed\", objRec.FileName, szDocumentJson) Then Return False
        Return objRec.Update()
    End Function

    ''' <summary>Keeps a document the service took, under Fiscal\Sent.</summary>
    Public Function AddNoError(ByVal szAppPath As String, ByVal szError As String, ByVal szDocumentJson As String, ByVal eDocumentType As Integer,
                               ByVal szClientId As String, ByVal szDocNo As String, ByVal lDocRevision As Long, ByVal lDocStartTime As Long,
                               ByVal eRequestedType As Integer) As Boolean
        Dim objRec As New cFiscalisationErrorsRec With {.ClientId = If(szClientId, String.Empty), .DocNo = If(szDocNo, String.Empty),
            .DocRevision = lDocRevision, .DocStartTime = lDocStartTime, .DocType = eRequestedType, .FileName = Guid.NewGuid.ToString("N") & ".json"}
        LogDocument(szAppPath, "Sent", szError, eDocumentType, objRec)
        Return KeepDocument(szAppPath & "Fiscal\Sent\", objRec.FileName, szDocumentJson)
    End Function

    Private Shared Sub LogDocument(ByVal szAppPath As String, ByVal szOutcome As String, ByVal szError As String, ByVal eDocumentType As Integer, ByVal objRec As cFiscalisationErrorsRec)
        cLog.Log(szAppPath, cLog.eLogType.eFiscal, "Fiscal Document " & szOutcome & ": Type " & eDocumentType & " (Requested " & objRec.DocType & ") Client " & objRec.ClientId &
                 " No " & objRec.DocNo & " Rev " & objRec.DocRevision & " Start " & objRec.DocStartTime & " File " & objRec.FileName &
                 If(String.IsNullOrEmpty(szError), String.Empty, " Error " & szError))
    End Sub

    Private Shared Function KeepDocument(ByVal szFolder As String, ByVal szFileName As String, ByVal szJson As String) As Boolean
        cUtilities.CreateFolder(szFolder)
        Return cUtilities.WriteToFile(szFolder & szFileName, If(szJson, String.Empty), False)
    End Function

End Class
