''' <summary>
''' Collects the length of a break taken during the shift that began at the given start time. It
''' stores the break as an offset between two Date fields that share the same base date. The
''' constructor applies the default break and the step size. The two buttons then move the break end
''' by that step. InitBreakValue recomputes BreakTimeSpan and the hh:mm label after every change.
''' </summary>
Public Class frmBreakDialog
    ''' <summary>
    ''' Both dates start from the same base, so their difference is exactly the chosen break length
    ''' and starts at zero.
    ''' </summary>
    Private m_dtBreakTime As Date = #1/1/1900#
    Private m_dtStart As Date = #1/1/1900#
    Private m_iInterval As Integer
    Dim m_dtSpan As TimeSpan

    Public ReadOnly Property BreakTimeSpan As TimeSpan
        Get
            Return m_dtSpan
        End Get
    End Property

    Sub New(objTAInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface, dtStartTime As Date)
        MyBase.New()
        InitializeComponent()

        Me.btnOK.Text = "Confirm"
        Me.lblTitle.Text = objTAInterface.Arguments
        Me.lblBreaktext.Text = "Please enter any break time taken since this shift started at"
        Me.lblBreakTime.Text = EposDatabase.cUtilities.FormatTime(dtStartTime, False) + " on " + EposDatabase.cUtilities.FormatLongDateString(dtStartTime)
        Me.lblConfirm.Text = "I confirm this is accurate and I understand this will be checked by management"

        ' A default of 30 moves the break end to base plus 30 minutes, so the dialog opens showing
        ' 00:30.
        If objTAInterface.DefaultBreakTime > 0 Then
            Me.m_dtBreakTime = m_dtBreakTime.AddMinutes(objTAInterface.DefaultBreakTime)
        End If

        Me.m_iInterval = objTAInterface.BreakInterval
        ' With no usable step size the buttons could not change the value, so they are hidden and
        ' the break stays at its default.
        If m_iInterval < 1 Then
            Me.FsButton1.Visible = False
            Me.FsButton2.Visible = False
        End If

        InitBreakValue()
    End Sub

    Private Sub InitBreakValue()
        ' Called after every change so that BreakTimeSpan always matches the label, for example 90
        ' minutes gives a span of 1:30:00.
        m_dtSpan = Me.m_dtBreakTime - Me.m_dtStart
        ' Only Hours and Minutes are shown, and Hours wraps at 24, so a span of 25 hours displays
        ' as 01:00.
        Me.lblBreakValue.Text = m_dtSpan.Hours.ToString.PadLeft(2, "0"c) + ":" + m_dtSpan.Minutes.ToString.PadLeft(2, "0"c)
    End Sub

    Private Sub frmBreakDialog_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub


    Private Sub frmBreakDialog_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub FsButton1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles FsButton1.MouseDown
        Me.m_dtBreakTime = Me.m_dtBreakTime.AddMinutes(Me.m_iInterval * -1)
        ' Clamping keeps the span from going negative: at 10 minutes with a step of 15, the result
        ' is 0 rather than minus 5.
        If Me.m_dtBreakTime < Me.m_dtStart Then
            Me.m_dtBreakTime = Me.m_dtStart
        End If
        InitBreakValue()
    End Sub

    Private Sub FsButton2_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles FsButton2.MouseDown
        ' There is no upper limit on the break length.
        Me.m_dtBreakTime = Me.m_dtBreakTime.AddMinutes(Me.m_iInterval)
        InitBreakValue()
    End Sub
End Class
