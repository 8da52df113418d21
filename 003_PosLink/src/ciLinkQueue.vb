''' <summary>
''' The queue of link records kept across restarts (for example WorldPay bills still being
''' monitored), read back by type. The queue lives in iLinkQueue.xml under the application path;
''' a record is keyed by its type and its two references.
''' </summary>
Public Class ciLinkQueue

    ''' <summary>
    ''' One queued record: its two references, value, transaction GUID and bill position.
    ''' </summary>
    Public Class ciLinkQueueRec

        Public Enum eType
            eWorldPaySend
        End Enum

        Public Property QueueType As eType
        Public Property Ref1 As Long
        Public Property Ref2 As String
        Public Property TransValue As Double
        Public Property TransGUID As String
        Public Property TransPOS As Integer

    End Class

    Private Shared ReadOnly m_objLock As New Object

    Private Shared ReadOnly Property QueueFile As String
        Get
            Return gblOptions.szAppPath & "iLinkQueue.xml"
        End Get
    End Property

    Private Shared Function Load() As List(Of ciLinkQueueRec)
        Try
            If IO.File.Exists(QueueFile) Then
                Using objStream As New IO.FileStream(QueueFile, IO.FileMode.Open, IO.FileAccess.Read)
                    Return CType(New Xml.Serialization.XmlSerializer(GetType(List(Of ciLinkQueueRec))).Deserialize(objStream), List(Of ciLinkQueueRec))
                End Using
            End If
        Catch ex As Exception
            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.General, "iLinkQueue Read Error: " & ex.Message)
        End Try
        Return New List(Of ciLinkQueueRec)
    End Function

    Private Shared Sub Save(ByVal arrRecs As List(Of ciLinkQueueRec))
        Try
            Using objStream As New IO.FileStream(QueueFile, IO.FileMode.Create, IO.FileAccess.Write)
                Call New Xml.Serialization.XmlSerializer(GetType(List(Of ciLinkQueueRec))).Serialize(objStream, arrRecs)
            End Using
        Catch ex As Exception
            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.General, "iLinkQueue Write Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>The queued records of one type.</summary>
    Public Function GetQueue(ByVal eQueueType As ciLinkQueueRec.eType) As ArrayList
        SyncLock m_objLock
            Return New ArrayList(Load().Where(Function(r) r.QueueType = eQueueType).ToList())
        End SyncLock
    End Function

    ''' <summary>Queues the record, or updates the one already queued under the same references.</summary>
    Public Sub AddUpdateItem(ByVal eQueueType As ciLinkQueueRec.eType, ByVal lRef1 As Long, ByVal szRef2 As String, ByVal dTransValue As Double, ByVal szTransGUID As String, ByVal iTransPOS As Integer)
        SyncLock m_objLock
            Dim arrRecs As List(Of ciLinkQueueRec) = Load()
            Dim objRec As ciLinkQueueRec = arrRecs.Find(Function(r) r.QueueType = eQueueType AndAlso r.Ref1 = lRef1 AndAlso r.Ref2 = szRef2)
            If objRec Is Nothing Then
                objRec = New ciLinkQueueRec With {.QueueType = eQueueType, .Ref1 = lRef1, .Ref2 = szRef2}
                arrRecs.Add(objRec)
            End If
            objRec.TransValue = dTransValue
            objRec.TransGUID = szTransGUID
            objRec.TransPOS = iTransPOS
            Save(arrRecs)
        End SyncLock
    End Sub

    Public Sub RemoveItem(ByVal eQueueType As ciLinkQueueRec.eType, ByVal lRef1 As Long, ByVal szRef2 As String)
        SyncLock m_objLock
            Dim arrRecs As List(Of ciLinkQueueRec) = Load()
            If arrRecs.RemoveAll(Function(r) r.QueueType = eQueueType AndAlso r.Ref1 = lRef1 AndAlso r.Ref2 = szRef2) > 0 Then Save(arrRecs)
        End SyncLock
    End Sub

End Class
