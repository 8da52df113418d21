''' <summary>
''' Shows a time (hours and minutes, on a 24 hour clock with Hr24) that the up and down buttons
''' beside it set; Time is the time as shown.
''' </summary>
Public Class gTimePicker
    Inherits UserControl
    Public Enum eTimeAMPM
        AM
    End Enum

    Public Property ButtonForeColor As Color
    Public Property TextAlign As HorizontalAlignment
    Public Property TimeAMPM As eTimeAMPM
    Public Property TimeColors As Object
    Public Property TrueHour As Boolean
    ''' <summary>
    ''' The picker starts in the 12 hour format with AM or PM, so Hr24 reads False until it is set.
    ''' </summary>
    Private m_objPicker As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .ShowUpDown = True, .Dock = DockStyle.Fill, .CustomFormat = "hh:mm tt"}

    Public Sub New()
        Me.Controls.Add(m_objPicker)
    End Sub

    Public Property Hr24 As Boolean
        Get
            ' Hr24 is read back from the format string instead of being stored, so it always
            ' matches what Time returns.
            Return m_objPicker.CustomFormat = "HH:mm"
        End Get
        Set(ByVal bValue As Boolean)
            m_objPicker.CustomFormat = If(bValue, "HH:mm", "hh:mm tt")
        End Set
    End Property

    Public Property Time As String
        Get
            ' Time uses the shown format, so 14:05 reads "02:05 PM" in 12 hour form and "14:05"
            ' with Hr24.
            Return m_objPicker.Value.ToString(m_objPicker.CustomFormat)
        End Get
        Set(ByVal szValue As String)
            Dim dtValue As Date
            ' Only the time of day is kept, on today's date; text that does not parse leaves the
            ' value as it was.
            If Date.TryParse(szValue, dtValue) Then m_objPicker.Value = Date.Today.Add(dtValue.TimeOfDay)
        End Set
    End Property

    Public Property TextFont As Font
        Get
            Return m_objPicker.Font
        End Get
        Set(ByVal objValue As Font)
            ' Nothing is ignored, so the picker always keeps a font.
            If objValue IsNot Nothing Then m_objPicker.Font = objValue
        End Set
    End Property

    Public Property TextForeColor As Color
        Get
            Return m_objPicker.ForeColor
        End Get
        Set(ByVal objValue As Color)
            m_objPicker.ForeColor = objValue
        End Set
    End Property

    Public Property TextBackColor As Color
        Get
            Return m_objPicker.BackColor
        End Get
        Set(ByVal objValue As Color)
            m_objPicker.BackColor = objValue
        End Set
    End Property
End Class
