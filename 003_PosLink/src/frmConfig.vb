Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports EposDatabase
Imports EposDatabase.EposDataSet
Imports EposComms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmConfig
    Inherits frmProgramBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label56 As Windows.Forms.Label
    Friend WithEvents comRearScreenJournalFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label35 As Windows.Forms.Label

    ' Flag to tell if a config for this POS already exists on file, or we are starting all on new from ROM

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on the disposing path. When called from the finalizer
        ' (disposing is False), other managed objects may already have been finalized and must not
        ' be touched. The field stays Nothing when the form holds no container-owned component, so
        ' the Nothing check is needed.
        If disposing AndAlso components IsNot Nothing Then
            ' This releases only the non-visual components registered in the container. Child
            ' controls such as the tab pages, combo boxes and input boxes are disposed through the
            ' form's Controls collection by the base class.
            components.Dispose()
        End If
        ' The base call must run on both paths and must come last. That way frmProgramBase and
        ' Form release the window handle and their own resources after the components above are
        ' gone. Leaving it out would leak the handle.
        MyBase.Dispose(disposing)
    End Sub

End Class
