' Declares the controls, worker threads, cursor, background image and startup state of a
' point-of-sale form that implements the single-instance enforcer interface. Dispose releases the
' held cursor first, then the designer component container, and always ends with the base Form
' dispose. Win32 message constants and a shared lock object are also kept here.
Imports System.Threading
Imports EposDatabase.cDatabaseAccess
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Control
Imports System
Imports EposDatabase.cAldafenDataSet

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmBase
  Inherits System.Windows.Forms.Form
  Implements SingleInstancing.SingleInstancing.ISingleInstanceEnforcer

#Region " Windows Form Designer generated code "

  'Form Overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    ' The cursor is released whether or not disposing is true, and any exception is swallowed so
    ' the remaining teardown still runs.
    If Not (m_objCursor Is Nothing) Then
      Try
        m_objCursor.Dispose()
      Catch ex As Exception
      End Try
      ' Clearing the field makes a repeated Dispose call skip this block.
      m_objCursor = Nothing
    End If
    Try
      ' The component container is disposed only on an explicit Dispose, not when called with
      ' disposing False.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      ' Placed in Finally so the base form is disposed even if components.Dispose throws.
      MyBase.Dispose(disposing)
    End Try

  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

#End Region


  ''' <summary>
  ''' WithEvents lets methods declared with Handles bind to these controls' events.
  ''' </summary>
  Friend WithEvents MainKeyboard As CustomControl.KeyboardControl
  Friend WithEvents FunctionBar As CustomControl.KeyboardControl
  Friend WithEvents CustomJournal1 As CustomControl.CustomJournal
  Friend WithEvents NumericKeyboard As CustomControl.KeyboardControl

  Friend WithEvents ReportViewer1 As CustomControl.ReportView
  Friend WithEvents StatusBar1 As CustomControl.StatusBarControl
  Friend WithEvents StatusBar2 As CustomControl.StatusBarControl
  Friend WithEvents MenuPad As CustomControl.Keypad
  Friend WithEvents TablePlan1 As CustomControl.TablePlan
  Friend WithEvents TablePlanKey1 As CustomControl.TablePlanKey
  Friend WithEvents QuickServiceKeyboard As CustomControl.KeyboardControl
  Friend WithEvents pnlProg As System.Windows.Forms.Panel
  Friend WithEvents ScreenSaver1 As CustomControl.ScreenSaver
  Friend WithEvents TerminalLock1 As CustomControl.TerminalLock
  Friend WithEvents ButtonOptionsList1 As CustomControl.ButtonOptionsList
  Friend WithEvents MenuGrid1 As CustomControl.KeyboardControl
  Friend WithEvents RoundedListview1 As CustomControl.RoundedListview

  ''' <summary>
  ''' Protected so derived forms can assign it; Dispose releases it.
  ''' </summary>
  Protected m_objCursor As System.Windows.Forms.Cursor
  Private m_InactiveThread As Thread
  Private m_UpdateAndLicenceCheckThread As Thread
  Private m_objBackImage As Image
  Private m_objArgs As cCommandLineArgs

#Region "Window Message Handling"

  ' Window Messages
  Private Const WM_COPYDATA As Int32 = &H4A
  ''' <summary>
  ''' Standard Win32 message identifiers.
  ''' </summary>
  Private Const WM_POWERBROADCAST As Int32 = &H218
  Private Const WM_SYSCOMMAND As Int32 = &H112
  Private Const WM_ENDSESSION As Int32 = &H16
  Private Const WM_INPUT As Int32 = &HFF
  Private Const WM_QUERYENDSESSION As Int32 = &H11
  ''' <summary>
  ''' Win32 value a window returns to refuse a power broadcast query.
  ''' </summary>
  Private Const BROADCAST_QUERY_DENY As Int32 = &H424D5144

#End Region

  Private m_objSplash As EposSplashScreen

  ''' <summary>
  ''' Shared, so one lock object is common to every frmBase instance.
  ''' </summary>
  Private Shared m_objExitAppLock As New Object


End Class
