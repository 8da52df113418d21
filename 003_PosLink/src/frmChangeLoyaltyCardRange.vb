''' <summary>
''' Dialog that adds or edits one card number range of a loyalty scheme. OK keeps the range, Abort
''' (delete) removes it from the list.
''' </summary>
Partial Public Class frmChangeLoyaltyCardRange
    Private m_objCurrentRec As EposDatabase.cLoyaltySchemeCardRangeRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As EposDatabase.cLoyaltySchemeCardRangeRec)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset

        ' A new record has not been stored yet, so there is nothing to delete.
        If m_bNewRecord Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If

        ' A new range starts empty, so the numbers keyed are the whole of it.
        If Not m_bNewRecord Then
            txtCardFrom.Text = CStr(m_objCurrentRec.m_lCardFrom)
            txtCardTo.Text = CStr(m_objCurrentRec.m_lCardTo)
        End If
    End Sub

    ''' <summary>
    ''' Writes the range into the record passed to the constructor.
    ''' </summary>
    Private Sub frmChangeLoyaltyCardRange_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        m_objCurrentRec.m_lCardFrom = EposDatabase.cUtilities.StringToLong(txtCardFrom.Text)
        m_objCurrentRec.m_lCardTo = EposDatabase.cUtilities.StringToLong(txtCardTo.Text)
    End Sub
End Class
