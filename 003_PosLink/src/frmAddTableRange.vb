Imports EposDatabase
Imports CustomControl

Public Class frmAddTableRange

    Private m_rstSeatingAreaZones As New cSeatingAreaTableZones

    Private m_ID As Long
    Private m_lAreaNo As Long
    Private m_objlstTableRanges As ListBoxEx

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Me.OnOKPressed, AddressOf frmForm_OnOKPressed
    End Sub

    Public Sub New(ByVal lID As Long, lAreaNo As Long, ByVal lstTableRanges As ListBoxEx)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_bDoesNotBroadcast = True

        m_ID = lID
        m_lAreaNo = lAreaNo

        m_objlstTableRanges = lstTableRanges

        m_rstSeatingAreaZones.Find("ID=" & m_ID, False)

        ' Hidden unless a row with this ID is found below, so a new range cannot be deleted.
        DELETEButtonVisible = False

        ' EOF after the Find means no range has this ID, so both boxes stay empty.
        If m_rstSeatingAreaZones.EOF = False Then
            txtTableFrom.Text = m_rstSeatingAreaZones.Fields("TableFrom")
            txtTableTo.Text = m_rstSeatingAreaZones.Fields("TableTo")
            DELETEButtonVisible = True
        End If

        m_rstSeatingAreaZones.Close()

        AddHandler Me.OnOKPressed, AddressOf frmForm_OnOKPressed
    End Sub

    Private Sub frmAddTableRange_OnDeletePressed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnDeletePressed
        ' Removes every row whose ID matches m_ID.
        m_rstSeatingAreaZones.DeleteALL("ID=" & m_ID)
    End Sub
End Class
