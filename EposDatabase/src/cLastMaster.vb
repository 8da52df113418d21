''' <summary>The terminal that was last the master terminal (the LastMaster table's one row), and when it became it.</summary>
Public Class cLastMaster
    Inherits cRecordset

    Public Sub New()
        MyBase.New("LastMaster")
    End Sub

    Public Shared Sub UpdateLastMaster(ByVal objMasterEcr As cECRRec)
        If objMasterEcr Is Nothing Then Exit Sub
        Dim objRs As New cLastMaster
        If objRs.Query("SELECT * FROM LastMaster", False) AndAlso Not objRs.EOF Then objRs.Edit() Else objRs.AddNew()
        objRs.SetFields("TerminalNo", objMasterEcr.EcrNo)
        objRs.SetFields("DateChanged", Date.Now)
        objRs.Update()
        objRs.Close()
    End Sub

    ' A terminal renumbered or removed is no longer the last master.
    Public Shared Sub RemoveLastMaster(ByVal iTerminalNo As Integer)
        Dim objRs As New cLastMaster
        objRs.Query("DELETE FROM LastMaster WHERE TerminalNo = @p0", False, iTerminalNo)
        objRs.Close()
    End Sub

End Class
