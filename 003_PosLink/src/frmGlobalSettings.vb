' Edits one group of global settings, chosen by the offset passed to LoadRecord. LoadRecord gets
' the matching interface object from cGlobalSettings, registers the form's fixed label and control
' pairs with it, then lets it fill them. SaveRecord and the OK handler hand the form back to that
' same object to write the values. The Test button opens a drawer test dialog only for the cash
' drawer group.
Imports System.IO.Ports
Imports CustomControl
Imports EposDatabase

Public Class frmGlobalSettings
    Inherits frmProgramBase
    Private m_rstGlobalSettings As New cGlobalSettings
    ''' <summary>
    ''' Set by LoadRecord. It stays Nothing when the offset has no matching interface, so SaveRecord
    ''' then writes nothing and Test does nothing.
    ''' </summary>
    Private m_objLoadedInterface As cGlobalSettings.cBaseGlobalSettingsRec = Nothing

   
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Function SaveRecord() As Boolean
        'save the record here!! 
        If m_objLoadedInterface IsNot Nothing Then
            SaveRecord = m_objLoadedInterface.SaveRecord(Me)
        Else
            ' With no interface loaded there is nothing to write, so saving reports success.
            Return True
        End If
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' Stays False when no interface exists for the offset.
        LoadRecord = False
        m_lCurrentOffset = lOffset
        ' The offset doubles as the settings type, so the title is set even when no interface is
        ' found.
        Title = cGlobalSettings.GetInterfaceDesc(CType(lOffset, cGlobalSettings.eGlobalSettingsType))
      
        m_objLoadedInterface = m_rstGlobalSettings.GetInterFace(m_lCurrentOffset)
        If m_objLoadedInterface IsNot Nothing Then
            m_objLoadedInterface.AddControl(lblCombo1, comCombo1)
            m_objLoadedInterface.AddControl(lblStringVal1, txtStringVal1)
            m_objLoadedInterface.AddControl(lblStringVal2, txtStringVal2)
            m_objLoadedInterface.AddControl(lblStringVal3, txtStringVal3)
            m_objLoadedInterface.AddControl(lblStringVal4, txtStringVal4)
            m_objLoadedInterface.AddControl(lblStringVal5, txtStringVal5)
            m_objLoadedInterface.AddControl(lblStringVal6, txtStringVal6)
            m_objLoadedInterface.AddControl(lblStringVal7, txtStringVal7)
            m_objLoadedInterface.AddControl(lblStringVal8, txtStringVal8)
            m_objLoadedInterface.AddControl(lblStringVal9, txtStringVal9)
            m_objLoadedInterface.AddControl(lblStringVal10, txtStringVal10)

            ' Passing Nothing as the label registers a control that has no caption.
            m_objLoadedInterface.AddControl(Nothing, btnTest)

            m_objLoadedInterface.AddControl(lblCombo2, comCombo2)
            m_objLoadedInterface.AddControl(lblCombo3, comCombo3)
            m_objLoadedInterface.AddControl(lblCombo4, comCombo4)

            m_objLoadedInterface.AddControl(Nothing, Flags1)

            m_objLoadedInterface.AddControl(lblColourVal1, txtColourVal1)
            m_objLoadedInterface.AddControl(lblColourVal2, txtColourVal2)

            LoadRecord = m_objLoadedInterface.LoadRecord(Me, lOffset)
        End If
    End Function

    Private Sub ShowMessage(ByVal szPrompt As String, ByVal szMsg As String)
        Dim pop As New frmMsgBox(szPrompt, szMsg)
        pop.initOK()
        ' Closes itself after a timeout of 10, as if the first button had been pressed.
        pop.SetAutoCloseTimeOut(10, frmPopupBase.eButtonSelected.eButton1)
        pop.ShowDialog()
        pop.Dispose()
    End Sub

    Private Sub Test()
        ' The stored offset is read as a settings type so it can be compared with eCashDrawer.
        Dim lFilter As cGlobalSettings.eGlobalSettingsType = m_lCurrentOffset
        If m_objLoadedInterface IsNot Nothing AndAlso lFilter = cGlobalSettings.eGlobalSettingsType.eCashDrawer Then
            Dim f As New frmTestDrawer
            f.ShowDialog()
            f.Dispose()
        End If
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Test()
    End Sub
End Class
