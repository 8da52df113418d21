''' <summary>
''' Dialog that adds or edits one time restriction record of the caller's list. OK keeps the record,
''' Abort (delete) removes it from the list.
''' </summary>
Partial Public Class frmChangeTimeRestriction
    Private m_objCurrentRec As EposDatabase.cTimeRestrictionsRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long
    Private m_eType As EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes
    Private m_bWantDescription As Boolean

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As EposDatabase.cTimeRestrictionsRec, ByVal eType As EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes, ByVal bWantDescription As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset
        m_eType = eType
        m_bWantDescription = bWantDescription

        ' A new record has not been stored yet, so there is nothing to delete.
        If m_bNewRecord Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If
    End Sub
End Class
