' Declares, for one part of a form built on the program base form, the tab pages, buttons,
' tri-state trees and combo boxes the designer wires up, plus three list handlers whose events the
' class can handle. Disposal releases the designer container before the base form.
Imports EposDatabase
Imports CustomControl

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmRoomSiteIDS
    Inherits PosLink.frmProgramBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnGetPMSMediaCodes As CustomControl.fsButton
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteItemMapping As CustomControl.fsButton
    Friend WithEvents btnAddItemMapping As CustomControl.fsButton
    Friend WithEvents treeItemMappings As CustomControl.TriStateTreeViewEx
    Friend WithEvents btnDeleteMadiaMapping As CustomControl.fsButton
    Friend WithEvents btnAddMediaMapping As CustomControl.fsButton
    Friend WithEvents treeMediaMappings As CustomControl.TriStateTreeViewEx
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comGuestLineHeaderFormat As CustomControl.ComboBoxEx2
    Friend WithEvents lblPaidOutPostingCode As Label
    Friend WithEvents comPaidOutPostingCode As CustomControl.ComboBoxEx2

    ''' <summary>
    ''' WithEvents lets Handles clauses in the class subscribe to each handler's events, and
    ''' reassigning a field moves those subscriptions to the new object.
    ''' </summary>
    Private WithEvents m_objShiftNumbersList As cListHandler
    Private WithEvents m_objPMSItemList As cListHandler
    Private WithEvents m_objPMSMediaList As cListHandler

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is disposed only when disposing is True and it is not Nothing, while the
        ' base call runs either way.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
