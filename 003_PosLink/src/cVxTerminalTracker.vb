''' <summary>
''' Tracks one Vx handheld terminal in an iLink session.
''' </summary>
Public Class cVxTerminalTracker
End Class
