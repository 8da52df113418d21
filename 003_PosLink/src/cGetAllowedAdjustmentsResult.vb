''' <summary>
''' Result of working out allowed adjustments: allowed adjustments, rewards to apply automatically,
''' a quantity and a notifications flag. Both ArrayLists are created with the instance.
''' </summary>
Public Class cGetAllowedAdjustmentsResult
    Public m_arrAllowedAdjustments As New ArrayList
    Public m_arrAutoApplyRewards As New ArrayList
    Public m_iQty As Integer
    Public m_bSetNotifications As Boolean

    ''' <summary>
    ''' One auto-apply adjustment, which can also serve as an IComparer. In a sort, the instance
    ''' passed as comparer supplies the order through SortOrder, and the records being sorted supply
    ''' the priorities.
    ''' </summary>
    Public Class cAutoApplyAdjustmentRec
        Implements IComparer
        Public Enum eSortOrder
            eNone
            eSortPriorityLowToHigh
            eSortPriorityHighToLow
        End Enum
        Private m_eSortOrder As eSortOrder
        Public Property SortOrder As eSortOrder
            Get
                Return m_eSortOrder
            End Get
            Set(value As eSortOrder)
                m_eSortOrder = value
            End Set
        End Property
        Public m_lAdjustmentNo As Long
        Public m_iProirity As Integer
        Public m_lQtyToUse As Long
        Public m_eType As EposDatabase.cTransItem.eLineTypes
        Public m_szRewardID As String
        Public m_iCost As Integer
        Public m_iMaxTriggerTimes As Integer
        Public m_szOrderID As String
        Public m_szUserID As String
        Public m_bMulti As Boolean

        ''' <summary>
        ''' Orders by m_iProirity. eSortPriorityHighToLow swaps the operands, and every other
        ''' setting, eNone included, sorts ascending. Priorities 1 and 5 give a negative result
        ''' ascending and a positive one descending. Both arguments must be this type, otherwise
        ''' ArgumentException is thrown, and a Nothing argument fails that check too.
        ''' </summary>
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            If Not (TypeOf x Is cAutoApplyAdjustmentRec And TypeOf y Is cAutoApplyAdjustmentRec) Then
                Throw New ArgumentException("Objects to compare must be of type 'cAutoApplyAdjustmentRec'")
            Else
                Dim x1 As cAutoApplyAdjustmentRec = CType(x, cAutoApplyAdjustmentRec)
                Dim y1 As cAutoApplyAdjustmentRec = CType(y, cAutoApplyAdjustmentRec)
                Select Case m_eSortOrder
                    Case eSortOrder.eSortPriorityLowToHigh
                        Return x1.m_iProirity.CompareTo(y1.m_iProirity)
                    Case eSortOrder.eSortPriorityHighToLow
                        Return y1.m_iProirity.CompareTo(x1.m_iProirity)
                    Case Else
                        Return x1.m_iProirity.CompareTo(y1.m_iProirity)
                End Select
            End If
        End Function
    End Class

End Class
