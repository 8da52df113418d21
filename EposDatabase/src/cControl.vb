''' <summary>
''' The terminal's running numbers (Control table: SeqType the kind's name, NextNo the next
''' number to issue, or a stored value such as the table wait time). The order numbers shown to
''' customers start again from 1 each business day.
''' </summary>
Public Class cControl
    Inherits cRecordset

    Private Shared ReadOnly m_objLock As New Object

    ''' <summary>The numbers that start again each business day.</summary>
    Private Shared ReadOnly m_arrDaily As ControlTypes() = {ControlTypes.eTicket, ControlTypes.eNextKioskOrderNo, ControlTypes.cOrderNumber,
                                                             ControlTypes.cOrderNumberCamefrom, ControlTypes.SeatingWebOrderNo, ControlTypes.eNextKV, ControlTypes.ManagerOrderNo}

    Public Sub New()
        MyBase.New("Control")
    End Sub

    Private Function FindType(ByVal eType As ControlTypes) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE SeqType=@p0", False, eType.ToString) AndAlso Not EOF
    End Function

    ''' <summary>The value stored for the kind, 0 when none is.</summary>
    Public Function GetNextNo(ByVal eType As ControlTypes) As Long
        SyncLock m_objLock
            Dim lValue As Long = If(FindType(eType), LongValue("NextNo"), 0)
            Close()
            Return lValue
        End SyncLock
    End Function

    ''' <summary>Stores lValue for the kind.</summary>
    Public Function UpDateNextNo(ByVal eType As ControlTypes, ByVal lValue As Long) As Boolean
        SyncLock m_objLock
            If FindType(eType) Then
                Edit()
            Else
                AddNew()
                SetFields("SeqType", eType.ToString)
            End If
            SetFields("NextNo", lValue)
            Dim bOK As Boolean = Update()
            Close()
            Return bOK
        End SyncLock
    End Function

    ''' <summary>Issues the kind's next number (1 the first time, and again after lMaxNo when one is given) and moves it on.</summary>
    Public Function NextNumber(ByVal eType As ControlTypes, Optional ByVal lMaxNo As Long = 0) As Long
        SyncLock m_objLock
            Dim lNext As Long = Math.Max(1, GetNextNo(eType))
            If lMaxNo > 0 AndAlso lNext > lMaxNo Then lNext = 1
            UpDateNextNo(eType, lNext + 1)
            Return lNext
        End SyncLock
    End Function

    ''' <summary>Starts the daily numbers again from 1 (at the end of the business day).</summary>
    Public Sub ResetDailyNextNos()
        For Each eType As ControlTypes In m_arrDaily
            UpDateNextNo(eType, 1)
        Next
    End Sub

    Public Enum ControlTypes
        BillNo
        cControlNextBillNumber
        cOrderNumber
        cOrderNumberCamefrom
        eAdyenTxSequence
        eBillingNumbers
        eBillNumbers
        eControlTillRoll
        eEFTSeqNo
        eFeedBackID
        eFiscalDocNo
        EFT_Refund7
        eNextFidelioPostingID
        eNextKioskOrderNo
        eNextKV
        enFidelioSequenceNo
        ePepperTxNo
        eTableWaitTime
        eTicket
        eTransactionId
        eWastage
        eWastageNumber
        KioskOrdersRef
        ManagerOrderNo
        NeonTransactionRefNo
        NetworkCommsID
        RoomPostingSequence
        SATN
        SeatingWebOrderNo
    End Enum

End Class
