' Builds the options tree for the PLU options entry chosen in the combo box, or clears the tree
' when no positive key is selected.
Imports EposDatabase
Imports EposComms.Constants
Imports EposComms.EPOSConstants

#Region " Eftpos Classes"
Partial Public Class frmPlus
	Inherits PosLink.frmProgramBase

	Private WithEvents m_objVariantsList As cListHandler

	Private Sub InitPluOptions()
        TreeGlobalFlags.ToggleChecks = True
        Dim lOptionsKey As Long
        If comPluOptionsList.SelectedItemData IsNot Nothing Then
            Try
                lOptionsKey = CLng(comPluOptionsList.SelectedItemData)
            Catch ex As Exception
                ' Selections that fail conversion become 0, so they are treated like no selection.
                lOptionsKey = 0
            End Try
        End If
        ' Zero or negative keys clear the tree instead of building it.
        If lOptionsKey > 0 Then
            m_rstPluCondimentOptionsHeader.BuildTree(lOptionsKey, m_lCurrentOffset, TreeGlobalFlags)
        Else
            TreeGlobalFlags.Clear()
        End If
	End Sub

End Class
#End Region
