Partial Public Class frmAllocateBioMetricDevice

    ''' <summary>
    ''' One finger's change made on the form: the clerk, the finger, whether it was assigned or
    ''' deleted, and the template file saved for an assignment.
    ''' </summary>
    Public Class cAssignment

        Public Enum eAllocMode
            eAssigned
            eDeleted
        End Enum

        Public m_lClerkID As Long
        Public m_lFingerID As Long
        Public m_eMode As eAllocMode
        Public m_szSavedFile As String

    End Class

End Class
