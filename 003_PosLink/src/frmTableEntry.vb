''' <summary>
''' Entry of the table or tab number to open. ReturnString holds the number on OK.
''' </summary>
Partial Public Class frmTableEntry
    Private m_bIsTabSwitch As Boolean
    Private m_objTrans As EposDatabase.cTransaction
    Private m_bSelectedFromTrackMaster As Boolean = False

    Public Sub New(ByVal bIsTabSwitch As Boolean, ByVal objTrans As EposDatabase.cTransaction)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_bIsTabSwitch = bIsTabSwitch
        m_objTrans = objTrans
    End Sub

    ''' <summary>
    ''' True when the number was picked from the track master list rather than keyed.
    ''' </summary>
    Public ReadOnly Property SelectedFromTrackMaster() As Boolean
        Get
            Return m_bSelectedFromTrackMaster
        End Get
    End Property
End Class
