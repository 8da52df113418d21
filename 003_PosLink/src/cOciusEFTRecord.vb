''' <summary>
''' The card terminal's summary of itself: connection, logon and PED state, terminal ID and software
''' version.
''' </summary>
Public Class cOciusEFTRecord
End Class
