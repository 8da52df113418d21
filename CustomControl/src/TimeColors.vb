''' <summary>
''' Fourteen settable Color properties, one for each named part of a clock display; any property
''' never set stays Color.Empty.
''' </summary>
Public Class TimeColors
    Public Property BackGround As Color
    Public Property Box As Color
    Public Property DisplayTime As Color
    Public Property FaceInner As Color
    Public Property FaceOuter As Color
    Public Property FrameInner As Color
    Public Property FrameOuter As Color
    Public Property Hour As Color
    Public Property HourHand As Color
    Public Property Minute As Color
    Public Property MinuteHand As Color
    Public Property MinutePlus As Color
    Public Property TimeAMPM_OFF As Color
    Public Property TimeAMPM_ON As Color
End Class
