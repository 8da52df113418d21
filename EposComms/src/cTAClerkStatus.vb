''' <summary>
''' The clock status of each clerk as this terminal last saw it, so a clock on can be checked
''' without asking the time and attendance service again.
''' </summary>
Public Class cTAClerkStatus

    Private Shared m_objStatus As New Hashtable

    Public Class cTAClerkStatusRec

        Public m_lClerkID As Long
        Public m_eStatus As eStatus = eStatus.eUnknown
        ''' <summary>False when the status came from a failed clock on or off, not from the service.</summary>
        Public m_bConfirmed As Boolean
        Public m_dtUpdated As Date

        Public Enum eStatus
            eUnknown = 0
            eClockedOff = 1
            eClockedOn = 2
            eClkOn = 2
        End Enum

        ''' <summary>True while the clerk is clocked on.</summary>
        Public ReadOnly Property CheckLogon() As Boolean
            Get
                Return m_eStatus = eStatus.eClockedOn
            End Get
        End Property
    End Class

    Public Shared Function GetClerkStatus(ByVal lClerkID As Long) As cTAClerkStatusRec
        SyncLock m_objStatus
            Dim objRec As cTAClerkStatusRec = CType(m_objStatus(lClerkID), cTAClerkStatusRec)
            If objRec Is Nothing Then
                objRec = New cTAClerkStatusRec
                objRec.m_lClerkID = lClerkID
            End If
            Return objRec
        End SyncLock
    End Function

    Public Shared Sub SetClerkStatus(ByVal szAppPath As String, ByVal lClerkID As Long, ByVal eNewStatus As cTAClerkStatusRec.eStatus, ByVal bConfirmed As Boolean, ByVal objThisEcr As cECRRec)
        Dim objRec As New cTAClerkStatusRec
        objRec.m_lClerkID = lClerkID
        objRec.m_eStatus = eNewStatus
        objRec.m_bConfirmed = bConfirmed
        objRec.m_dtUpdated = Date.Now
        SyncLock m_objStatus
            m_objStatus(lClerkID) = objRec
        End SyncLock
        cLog.Log(szAppPath, cLog.eLogType.eComms, "TA Clerk " & lClerkID & " Status " & eNewStatus.ToString & If(bConfirmed, String.Empty, " (unconfirmed)") & If(objThisEcr Is Nothing, String.Empty, " On " & objThisEcr.EcrNo))
    End Sub

End Class
