' Builds the short labels offered for payment for one tracked bill. AddTrack must run first to
' load m_objTrackRec, because AddTrans reads its type and offset. AddTrans then keeps the
' transaction and asks FormatBillString for a label: one for each part that is not cashed off when
' the transaction has several parts, or one for the whole transaction otherwise. Each non-empty
' label becomes a PaymentSenseItem in PaySenseLines. A maximum length of zero or less means no
' limit.
Imports EposDatabase

Public Class cPaymentSenseCloudBillItem
    Public m_objTrackRec As cTrackMasterRec
    Public m_iCustomerCount As Integer
    Public m_szCustomer As String
    Public m_objTrans As cTransaction
    Private m_arrPaySenseLines As ArrayList

    Public Sub New()
        m_arrPaySenseLines = New ArrayList
    End Sub

    Public Sub AddTrack(rstTracking As cTrackingMaster)
        m_objTrackRec = New cTrackMasterRec()
        m_objTrackRec.InitFromDatabase(rstTracking)

    End Sub

    ''' <summary>
    ''' A clerk bill uses the cached clerk description, but falls back to "CLK" plus the offset when
    ''' the description is missing, empty or numeric, or starts with CLK, TBL or TAB. A table uses
    ''' the bare offset and a tab uses "TAB" plus the offset; any other track type gives an empty
    ''' label. A positive part position is added as "/position", and a result longer than imaxLen
    ''' becomes empty rather than being cut.
    ''' </summary>
    Public Function FormatBillString(objTrans As cTransaction, iTransPOS As Integer, imaxLen As Integer) As String
        Dim szValue As String
        szValue = String.Empty

        Select Case objTrans.TrackType

            Case cTransaction.eTrackType.Clerk
                ' For a clerk bill only positions 0 and 1 can get a label; any higher part returns
                ' empty and so adds no item.
                If iTransPOS > 1 Then
                    szValue = ""
                    Return szValue
                End If
                Dim rstC As cClerkRec
                Dim rstClerk As New cClerk
                rstC = rstClerk.FindCache(objTrans.Offset)
                If rstC IsNot Nothing Then
                    If rstC.Description.Length > 0 Then
                        If cUtilities.isStringNumber(rstC.Description) Then
                            szValue = "CLK" & objTrans.Offset
                        Else
                            Dim bUseId As Boolean = False
                            If rstC.Description.ToUpper.StartsWith("CLK") Then bUseId = True
                            If rstC.Description.ToUpper.StartsWith("TBL") Then bUseId = True
                            If rstC.Description.ToUpper.StartsWith("TAB") Then bUseId = True
                            If bUseId Then
                                szValue = "CLK" & objTrans.Offset
                            Else
                                szValue = rstC.Description
                                If imaxLen > 0 Then
                                    If szValue.Length > imaxLen Then
                                        ' The description is cut before the suffix is added, so
                                        ' the suffix can still push it over the limit. With max
                                        ' 10, "Restaurant" at position 1 becomes "Restaurant/1"
                                        ' (12 chars) and is then emptied.
                                        szValue = Mid(szValue, 1, imaxLen)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        szValue = "CLK" & objTrans.Offset
                    End If
                Else
                    szValue = "CLK" & objTrans.Offset
                End If


            Case cTransaction.eTrackType.Table
                szValue = objTrans.Offset

            Case cTransaction.eTrackType.Tab
                szValue = "TAB" & objTrans.Offset
        End Select

        If szValue.Length > 0 Then
            If iTransPOS > 0 Then
                szValue = szValue & "/" & iTransPOS
            End If

            If imaxLen > 0 Then
                If szValue.Length > imaxLen Then
                    ' For example, tab offset 12 at part 3 with max 6 gives "TAB12/3" (7 chars),
                    ' so the label is dropped.
                    szValue = String.Empty
                End If
            End If

        End If

        Return szValue
    End Function

    ''' <summary>
    ''' Requires AddTrack to have run, since m_objTrackRec is read without a null check. Each call
    ''' adds items to PaySenseLines without clearing earlier ones.
    ''' </summary>
    Public Sub AddTrans(objTrans As cTransaction, iMaxLen As Integer)
        m_objTrans = objTrans
        Dim szVal As String
        szVal = String.Empty
        If m_objTrans IsNot Nothing Then
            Dim rstT As New cClerk
            Dim rstC As cClerkRec
            Dim szCustomerName As String
            szCustomerName = String.Empty
            If m_objTrackRec.m_Type = cTransaction.eTrackType.Clerk Then
                rstC = rstT.FindCache(m_objTrackRec.m_Offset)
                If rstC IsNot Nothing Then
                    szCustomerName = rstC.Description
                    If iMaxLen > 0 Then
                        If szCustomerName.Length > iMaxLen Then
                            szCustomerName = Mid(szCustomerName, 1, iMaxLen)
                        End If
                    End If
                Else
                    szCustomerName = m_objTrackRec.TypeString
                End If
            Else
                szCustomerName = m_objTrackRec.TypeString
            End If
            If szCustomerName.Length = 0 Then
                szCustomerName = m_objTrackRec.TypeString
            End If
            If m_objTrans.TotalTransactionCount > 1 Then

                For i = 0 To (m_objTrans.Transactions.Items.Count - 1)
                    Dim objTransPos As cTransactionItems
                    objTransPos = m_objTrans.Transactions.Item(i)
                    Dim szTransPos As String
                    Dim iTransPos As Integer
                    szTransPos = m_objTrans.Transactions.GetKey(i)
                    ' The collection key becomes the part position. A key that cannot be converted
                    ' falls back to 0, so that part gets no "/position" suffix.
                    Try
                        iTransPos = szTransPos
                    Catch ex As Exception
                        iTransPos = 0
                    End Try


                    ' Only parts not yet cashed off are listed, so parts that are already paid get
                    ' no label.
                    If objTransPos.CashedOff = False Then

                        szVal = FormatBillString(m_objTrans, iTransPos, iMaxLen)
                        If szVal.Length > 0 Then
                            Me.m_arrPaySenseLines.Add(New PaymentSenseItem(szVal, m_objTrans.TrackType, m_objTrans.Offset, iTransPos, iMaxLen))
                        End If
                    End If
                Next

            Else

                ' A single transaction uses position 0, so its label has no suffix.
                szVal = FormatBillString(m_objTrans, 0, iMaxLen)
                If szVal.Length > 0 Then
                    Me.m_arrPaySenseLines.Add(New PaymentSenseItem(szVal, m_objTrans.TrackType, m_objTrans.Offset, 0, iMaxLen))
                End If

            End If
        End If

    End Sub

    Public ReadOnly Property TrackRec As cTrackMasterRec
        Get
            Return m_objTrackRec
        End Get
    End Property


    ''' <summary>
    ''' Returns a fixed date of 1 Jan 1900 when AddTrack has not loaded a track record.
    ''' </summary>
    Public ReadOnly Property TimeBillPrinted As DateTime
        Get
            If m_objTrackRec IsNot Nothing Then
                Return m_objTrackRec.m_dtTimeBillPrinted
            End If
            Return New DateTime(1900, 1, 1)
        End Get
    End Property

    Public ReadOnly Property PaySenseLines As ArrayList
        Get
            Return m_arrPaySenseLines
        End Get
    End Property

    ''' <summary>
    ''' One label shown for payment, together with the track type, offset and part position needed
    ''' to find the bill again. The constructor cuts the description to iMaxLen before passing it to
    ''' cUtilities.FixJsonChars.
    ''' </summary>
    Public Class PaymentSenseItem
        Public m_szDesc As String = ""
        Public m_eTrackType As cTransaction.eTrackType
        Public m_lOffset As Long
        Public m_iTransPos As Integer

        Public Sub New(szDesc As String, eType As cTransaction.eTrackType, lOffset As Long, iTransPos As Integer,
                       iMaxLen As Integer)
            m_szDesc = szDesc
            If iMaxLen > 0 Then
                If m_szDesc.Length > iMaxLen Then
                    m_szDesc = Mid(m_szDesc, 1, iMaxLen)
                End If
            End If
            cUtilities.FixJsonChars(m_szDesc)
            m_eTrackType = eType
            m_lOffset = lOffset
            m_iTransPos = iTransPos
        End Sub
    End Class
End Class
