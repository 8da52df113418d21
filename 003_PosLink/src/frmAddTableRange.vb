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

    ''' <summary>
    ''' Stores the range: the row with this ID is changed, or a new row is added to the area when
    ''' none has it (a new range opens with ID -1). A first table past the last keeps the form open.
    ''' </summary>
    Private Sub frmForm_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs)
        Dim lTableFrom As Long = cUtilities.StringToLong(txtTableFrom.Text)
        Dim lTableTo As Long = cUtilities.StringToLong(txtTableTo.Text)
        If lTableFrom > lTableTo Then
            ShowError("Error", cUsrTxt.Txt("Table From Must Not Be After Table To"))
            e.Cancel = True
            Exit Sub
        End If

        ' Every row is read and the one with this ID looked for, so the query carries no value.
        m_rstSeatingAreaZones.Find(String.Empty, False)
        While m_rstSeatingAreaZones.EOF = False AndAlso m_rstSeatingAreaZones.LongValue("ID") <> m_ID
            m_rstSeatingAreaZones.MoveNext()
        End While
        If m_rstSeatingAreaZones.EOF Then
            m_rstSeatingAreaZones.AddNew()
            m_rstSeatingAreaZones.SetFields("AreaNo", m_lAreaNo)
        Else
            m_rstSeatingAreaZones.Edit()
        End If
        m_rstSeatingAreaZones.SetFields("TableFrom", lTableFrom)
        m_rstSeatingAreaZones.SetFields("TableTo", lTableTo)
        m_rstSeatingAreaZones.Update()
        m_rstSeatingAreaZones.Close()
        m_rstSeatingAreaZones.RemoveCacheRec(m_ID)
    End Sub

    Private Sub frmAddTableRange_OnDeletePressed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnDeletePressed
        ' Removes every row whose ID matches m_ID.
        m_rstSeatingAreaZones.DeleteALL("ID=" & m_ID)
    End Sub
End Class
