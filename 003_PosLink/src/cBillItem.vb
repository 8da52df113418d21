' Turns one tracking record and its transaction into paired output lines. AddTrack must run first
' to load the tracking record. AddTrans then builds a short description and appends one "BI" send
' line plus one Chr(4)-separated line per uncashed sub-transaction, or a single pair with ID zero
' when the transaction count is at most one. Callers read the two parallel lists through SendLines
' and PaySenseLines, and TotalLines counts only the send lines.
Imports EposDatabase
Public Class cBillItem

    Public m_objTrackRec As cTrackMasterRec
    Public m_iCustomerCount As Integer
    Public m_szCustomer As String    'Look up Agent or Room name

    Public m_objTrans As cTransaction    'Pointer to transaction.
    Private m_arrSendLines As New ArrayList
    Private m_arrPaySenseLines As New ArrayList

    Public Sub New()
    End Sub
    Public ReadOnly Property TotalLines() As Integer
        Get
            Return m_arrSendLines.Count
        End Get
    End Property
    ''' <summary>
    ''' Replaces any earlier record on each call, and must come before AddTrans, which reads
    ''' m_objTrackRec without a null check.
    ''' </summary>
    Public Sub AddTrack(ByVal rstTracking As cTrackingMaster)
        m_objTrackRec = New cTrackMasterRec
        m_objTrackRec.InitFromDatabase(rstTracking)
    End Sub
    Public Sub AddTrans(ByVal objTrans As cTransaction)

        Dim strID As String = String.Empty
        m_objTrans = objTrans
        If Not (m_objTrans Is Nothing) Then
            Dim objClerk As New cClerk
            Dim rstClerk As cClerkRec
            Dim strTransDesc As String = String.Empty

            ' Clerk tracks show the clerk's cached description cut to 10 characters, and other
            ' track types show TypeString.
            If (m_objTrackRec.m_Type = cTransaction.eTrackType.etClerkTrack) Then
                rstClerk = objClerk.FindCache(m_objTrackRec.m_Offset)
                If Not (rstClerk Is Nothing) Then
                    strTransDesc = rstClerk.Description
                    If strTransDesc.Length > 10 Then strTransDesc = Mid$(strTransDesc, 1, 10)
                Else
                    strTransDesc = m_objTrackRec.TypeString
                End If
            Else
                strTransDesc = m_objTrackRec.TypeString
            End If

            ' A clerk whose description is empty also falls back to TypeString.
            If strTransDesc.Length = 0 Then strTransDesc = m_objTrackRec.TypeString
            If (m_objTrans.TotalTransactionCount > 1) Then
                Dim oItem As cTransactionItems
                Dim iKey As String
                Dim iTransID As Integer

                For i As Integer = 0 To m_objTrans.Transactions.Items.Count - 1
                    oItem = CType(m_objTrans.Transactions.Item(i), cTransactionItems)
                    iKey = CStr(m_objTrans.Transactions.GetKey(i))
                    Try
                        ' Keys are numeric strings shifted up by one, so key "2" gives 3. A key
                        ' that does not convert gives 0, and its item is skipped.
                        iTransID = CInt(iKey) + 1
                    Catch ex As Exception
                        iTransID = 0
                    End Try

                    If (iTransID > 0) Then
                        'Version 3.0, Add A Unique ID To Each Tracking Row To Link To The Creditor File.
                        If (oItem.CashedOff = False) Then
                            ' The ID is string concatenation, not addition, so m_lID 57 with
                            ' transaction 3 gives "573".
                            strID = m_objTrackRec.m_lID & CStr(iTransID)
                            Me.m_arrSendLines.Add("BI," & strID & "," & strTransDesc & "/" & iTransID)
                            Me.m_arrPaySenseLines.Add(m_objTrans.TrackType & Chr(4) & m_objTrans.Offset & Chr(4) & iTransID)
                        End If
                    End If
                Next
            Else
                ' The ID suffix is "0", and the description carries no "/n" suffix in this branch.
                strID = m_objTrackRec.m_lID & "0" 'Transaction ID Of Zero.
                Me.m_arrSendLines.Add("BI," & strID & "," & strTransDesc)
                Me.m_arrPaySenseLines.Add(CInt(m_objTrans.TrackType) & Chr(4) & m_objTrans.Offset & Chr(4) & "0")
            End If
        End If
    End Sub
    Public ReadOnly Property TrackRec() As cTrackMasterRec
        Get
            Return m_objTrackRec
        End Get
    End Property

    ''' <summary>
    ''' 1 January 1900 stands for "no track record loaded".
    ''' </summary>
    Public ReadOnly Property TimeBillPrinted() As Date
        Get
            If (m_objTrackRec Is Nothing = False) Then
                Return m_objTrackRec.m_dtTimeBillPrinted
            Else
                Return New Date(1900, 1, 1)
            End If
        End Get
    End Property
    Public ReadOnly Property SendLines() As ArrayList
        Get
            Return m_arrSendLines
        End Get
    End Property
    Public ReadOnly Property PaySenseLines() As ArrayList
        Get
            Return m_arrPaySenseLines
        End Get
    End Property

End Class
