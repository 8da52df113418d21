' Lets the user pick a screen brightness from 1 to 100 and applies each pick at once. The level
' read in the constructor is kept so that Cancel can restore it, while OK leaves the last pick in
' place. BightnessLevel gives the level in effect when the form closes.
Imports CustomControl
Imports EposDatabase
Public Class frmSetBrightness
    Public m_objCurrentBrightness As cUtilities.cMonitorBrightnessLevel
    Private m_iBightnessLevel As Integer

    Public Sub New()

        InitializeComponent()


        ' This snapshot is the value that Cancel restores.
        m_objCurrentBrightness = cUtilities.MonitorBrightnessLevel

        UpDownEx1.MaxDropItems = 100

        UpDownEx1.InitRange(1, 100)
        UpDownEx1.Value = m_objCurrentBrightness.m_iCurrentBrightNess
        m_iBightnessLevel = m_objCurrentBrightness.m_iCurrentBrightNess

    End Sub

    Public Property BightnessLevel() As Integer
        Get
            Return m_iBightnessLevel
        End Get
        Set(ByVal value As Integer)

            m_iBightnessLevel = value
        End Set
    End Property

    Private Sub UpDownEx1_onButtonPressed(ByVal sender As System.Object, ByVal e As CustomControl.UpDownEx.UpDownExArgs) Handles UpDownEx1.onButtonPressed
        ' The picked level comes from the item's ItemData and is applied immediately, before OK is
        ' pressed.
        m_iBightnessLevel = CInt(e.ItemData)
        cUtilities.SetBrightness(m_iBightnessLevel)
    End Sub

    Private Sub frmSetBrightness_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        cUtilities.SetBrightness(m_objCurrentBrightness.m_iCurrentBrightNess)
        m_iBightnessLevel = m_objCurrentBrightness.m_iCurrentBrightNess
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmSetBrightness_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub
End Class
