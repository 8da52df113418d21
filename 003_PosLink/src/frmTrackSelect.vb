''' <summary>
''' Lets the clerk choose one of several tracks that answer the same request (the tracking server
''' holds more than one). The list shows each track's name, where it is open and its total;
''' SelectedItem is the chosen EposDatabase.cTrackMasterRec.
''' </summary>
Public Class frmTrackSelect
    Inherits frmListSelection

    Public Sub New(ByVal objTracks As Collection)
        MyBase.New()
        Title = cUsrTxt.Txt("Select Track")
        ShowHeaders = True
        AddCol(1, "XXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Track"))
        AddCol(2, "XXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Status"))
        AddCol(3, "999999.99", cUsrTxt.Txt("Total"), StringAlignment.Far)
        For Each objTrack As EposDatabase.cTrackMasterRec In objTracks
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            objItem.ItemData = objTrack
            objItem.SetItem(1, 1, objTrack.TrackDescription)
            If objTrack.m_iOnEcr > 0 Then
                objItem.SetItem(2, 1, cUsrTxt.Txt("Open On Terminal") & ": " & objTrack.m_iOnEcr)
            Else
                objItem.SetItem(2, 1, cUsrTxt.Txt("Available"))
            End If
            objItem.SetItem(3, 1, EposDatabase.cUtilities.FormatVal(objTrack.m_dSubTotal))
            AddItem(objItem)
        Next
    End Sub
End Class
